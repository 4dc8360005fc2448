namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.IO.Ports;
    using System.Threading;
    using System.Timers;
    using LANNONOR.ComPort;

    /// <summary>
    /// For communication with Rotators that do not allow automatic
    /// reporting of their direction, we poll them at 1 Hz and raise
    /// the HeadingChanged(double) event. This support is in the
    /// Events class.
    /// </summary>
    /// <remarks>
    /// Abstract base class for rotors. This is the base class for rotors
    /// that can be connected through an RS232 COM port. A rotor has the
    /// following codified operations that must be supported.
    ///      * aim(double deg)
    ///          Aims the rotor at the given heading, where North is
    ///          0 degrees and compass angles increase in a clockwise
    ///          direction. Degrees are in the range [0-360).
    ///      * stop()
    ///          Stop the rotor immediately. No action if the compass
    ///          is not rotating at the time this message is sent.
    ///      * poll
    ///          Start and stop the polling of the position of the rotor.
    /// A virtual function <code>OnSetup()</code> allows for the initializations.
    /// It is called automatically in the base class after the read timeout,
    /// the reverse flag, the Comm and the caption have been set in Setup().
    /// A virtual function <code>_Read()</code> needs to be implemented to
    /// poll the current direction the rotor is pointed at.
    /// The Setup checks whether the serial port can be opened, and sets
    /// an error message in the 'ErrorMessage' member and returns 'false'
    /// if it cannot. 'true' is returned if the port can be opened. 
    /// <see cref="RotorEZ"/>
    /// <see cref="RotorEZ.Aim(double)"/>
    /// <see cref="RotorEZ.Stop()"/>
    /// <see cref="RotorBase.Read()"/>
    /// </remarks>
    public abstract class RotorBase : IDisposable
    {
        /// <summary>
        /// True adds 180 degrees to every aim and subtracts it from every reading.
        /// </summary>
        public bool IsReverse;
        public bool IsReadable;
        /// <summary>
        /// Site offset, added when aiming and subtracted when reading, so headings reported to
        /// clients stay in the caller's frame.
        /// </summary>
        public double Offset;
        /// <summary>
        /// Raw rotor frame with offset and reverse applied; it holds both the aim target and the
        /// last reading.
        /// </summary>
        public double Last_Set_Dir;
        protected RotorBase()
        {
        }

        /// <summary>
        /// Passed to Pool.Setup to request an exclusive port; subclasses clear it in their
        /// constructor when they share the port.
        /// </summary>
        protected bool exclusive = true;
        public string Caption = "";
        public string ErrorMessage = "";
        public int ReadTimeout = 500;

        /// <summary>
        /// 'Comm' object that has access to the serial port to use.
        /// </summary>        
        /// <remarks>Generally, Comms are shared in LOG-LANNONOR, so you 
        /// should only wrap this object in a using() block, and call 
        /// Dispose within.</remarks>
        public ILibrary Comm { get; private set; }

        protected Pool pooledPort;
        private Events _EventHandler = new Events();
        private Thread aimingThread;

        private System.Timers.Timer pollTimer;
        private bool _poll;
        public bool Poll
        {
            get { return _poll; }
            set
            {
                // Non-readable rotors ignore the request, so Poll stays false for them.
                if (IsReadable == false) return;

                _poll = value;
                if (_poll == true)
                {
                    // Reads once right away so clients get a heading now instead of after the
                    // first second.
                    double? Result;
                    Result = _Read();
                    if (Result != null)
                    {
                        Last_Set_Dir = (double)Result;
                        _EventHandler.SendHeading(
                            mod(Last_Set_Dir - Offset - (IsReverse ? 180.0 : 0.0), 360.0));
                    }
                    // Setting true again keeps the timer already running.
                    if (pollTimer != null) return;
                    pollTimer = new System.Timers.Timer(1000);
                    pollTimer.Elapsed += onPollTimer;
                    pollTimer.Enabled = true;
                }
                else
                {
                    // Unhooks and disposes the timer so no further Elapsed callbacks reach this
                    // object.
                    if (pollTimer != null)
                    {
                        pollTimer.Enabled = false;
                        pollTimer.Elapsed -= onPollTimer;
                        pollTimer.Dispose();
                        pollTimer = null;
                    }
                }
            }
        }

        public Events EventHandler
        {
            get { return _EventHandler; }
        }


        /// <summary>
        /// Setup a COM port for this rotor
        /// </summary>
        /// <param name="portName">Name of the serial port e.g.
        /// COM1</param>
        /// <param name="baud">COM port baud rate</param>
        /// <param name="stopbits">COM port stop bits</param>
        /// <param name="descr">Important! What is shown
        /// after setup using <b>Caption</b>.</param>
        /// <param name="reverse">True to reverse the direction
        /// of this rotator by 180 degrees
        /// </param><param name="UseOverlappedIO">As the name suggests</param>
        /// <returns>True if successful setup of the COM port</returns>
        public bool Setup(
            string portName, 
            Int16 baud, 
            double stopbits,
            string descr, 
            bool reverse,
            bool UseOverlappedIO = false)
        {
            // A new Pool is made on every Setup call.
            pooledPort = new Pool();

            if (pooledPort.Setup(
                portName, 
                baud, 
                stopbits, 
                descr, 
                false,
                false, 
                exclusive, 
                UseOverlappedIO))
            {
                // The timeout, reverse flag, Comm and caption are all set before OnSetup, so
                // subclasses can use them there.
                pooledPort.Library.Port.ReadTimeout = ReadTimeout;
                IsReverse = reverse;
                Comm = pooledPort.Library;
                Caption = descr;
                this.OnSetup();
                return true;
            }
            else
            {
                ErrorMessage = pooledPort.ErrorMsg;
                return false;
            }
        }

        /// <summary>
        /// Null implementation
        /// </summary>
        protected virtual void OnSetup()
        {
        }

        /// <summary>
        /// Aim rotator at a direction
        /// </summary>
        /// <param name="deg">Direction</param>
        internal abstract void Aim(double deg);

        /// <summary>
        /// Read result from rotator: null implementation
        /// </summary>
        /// <returns></returns>
        protected virtual double? _Read() { return null; }


        /// <summary>
        /// Stop the rotator now!
        /// </summary>
        public abstract void Stop();

        /// <summary>
        /// Aim along the short path; the rotator is driven on its own thread
        /// </summary>
        /// <param name="deg">Direction to aim at</param>
        /// <param name="pOffset">Offset at this site</param>
        public void Aim_Short(double deg, double pOffset)
        {
            // Stored so that later readings are converted back to the caller's frame with the same
            // offset.
            this.Offset = pOffset;
            // Converts to the rotor frame in [0,360), e.g. deg 350, offset 20, reversed gives 190.
            Last_Set_Dir = mod(deg + pOffset +
                (IsReverse ? 180 : 0), 360);
            // Kept apart, as a poll before the pause below overwrites Last_Set_Dir with the reading.
            double target = Last_Set_Dir;

            // Aim may block or sleep, so it runs off the caller's thread while polling is paused
            // to avoid interleaving on the port.
            aimingThread = new Thread(new ThreadStart(
                            delegate
                            {
                                if (_poll == true)
                                {
                                    pollTimer.Stop();
                                }
                                Aim(target);
                                if (_poll == true)
                                {
                                    pollTimer.Start();
                                }
                            }));
            aimingThread.Start();
        }

        public void Aim_Long(double deg, double pOffset)
        {
            this.Offset = pOffset;
            // Long path is the short-path heading plus 180, e.g. deg 30 with offset 0 gives 210.
            Last_Set_Dir = mod(deg + pOffset +
                (IsReverse ? 180 : 0) + 180, 360);
            double target = Last_Set_Dir;

            aimingThread = new Thread(new ThreadStart(
                            delegate
                            {
                                if (_poll == true)
                                {
                                    pollTimer.Stop();
                                }

                                Aim(target);

                                if (_poll == true)
                                {
                                    pollTimer.Start();
                                }
                            }));
            aimingThread.Start();
        }

        /// <summary>
        /// Synchronous read routine to return the rotator's
        /// current direction setting
        /// </summary>
        /// <returns>The direction matching the rotator setting. E.g., 73
        /// means the rotator is pointing North-East. North is 
        /// zero degrees, increasing in a clockwise direction. 
        /// -Returns -999 if the rotator is not capable of communicating
        /// a current setting, or in the event of an error.</returns>        
        public double Read()
        {
            // -999 stands for "no heading" to callers, both for non-readable rotors and for failed
            // reads.
            if (IsReadable == false)
            {
                return -999.0;
            }

            // The poll timer is paused so this read does not share the port with a poll read.
            if (_poll == true)
            {
                pollTimer.Stop();
            }

            double? Result;
            Result = _Read();
            if (_poll == true)
            {
                pollTimer.Start();
            }

            if (Result == null)
            {
                return -999.0;
            }

            Last_Set_Dir = (double)Result;

            // Converted back to the caller's frame, e.g. raw 190, offset 20, reversed gives 350.
            return mod(Last_Set_Dir - Offset - (this.IsReverse ? 180.0 : 0.0), 360.0);
        }


        /// <summary>
        /// Dispose poll timer
        /// </summary>
        public void Dispose()
        {
            // Turning polling off before releasing the port means no timer callback reads from a
            // disposed port.
            if (this._poll) this.Poll = false;
            if (this.pooledPort != null) this.pooledPort.Dispose();
        }

        /// <summary>
        /// Called on every poll interval, in its own thread. We therefore
        /// need to perform any thread syncronisation in here.
        /// </summary>
        /// <param name="source">Objeect triggering thie event</param>
        /// <param name="e">Event parameters</param>
        private void onPollTimer(object source, EventArgs e)
        {
            double? direction;
            direction = _Read();
            // The event is raised only when the heading actually changes, so a still rotor sends
            // no events.
            if (direction != null && direction != Last_Set_Dir)
            {
                Last_Set_Dir = (double)direction;
                _EventHandler.SendHeading(
                    mod(Last_Set_Dir - Offset - (IsReverse ? 180.0 : 0.0), 360.0));
            }
        }

        /// <summary>
        /// Utility method to make the correct modulo of a number.
        /// </summary>
        /// <param name="x">Enter a negative value of x and you will
        /// get a correct result e.g. x=-5, m = 360, result = 355</param>
        /// <param name="m">The modulo</param>
        /// <returns></returns>
        private double mod(double x, double m)
        {
            // The C# % operator keeps the sign of x, so a negative remainder is shifted up by m,
            // e.g. -5 becomes 355.
            double r = x % m;
            return r < 0 ? r + m : r;
        }
    }
}
