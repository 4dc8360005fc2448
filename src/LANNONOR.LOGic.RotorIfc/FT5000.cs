namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.ComponentModel;
    using System.IO.Ports;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.Diagnostics;

    /// <summary>
    /// Interface for FT5000 rotator
    /// </summary>
    public class FT5000 : RotorBase
    {
        /// <summary>
        /// Polls continually after setup, and _Read only returns the value this worker stores.
        /// </summary>
        private BackgroundWorker monitorDirection; // Created once in OnSetup
        private BackgroundWorker monitorAiming; // Only created when Aiming is necessary
        private volatile bool clockwise = false;
        /// <summary>
        /// Volatile because the monitor thread writes it while Aim and _Read read it on other
        /// threads.
        /// </summary>
        private volatile int LastDirection = 0;

        /// <summary>
        /// Tolerance window to consider the rotor has stopped
        /// </summary>
        const int TOLERANCEWINDOW = 10;

        /// <summary>
        /// The rotor should be re-polled at this interval
        /// </summary>
        const int POLLINTERVAL = 1000; // in milliseconds = 1 second

        /// <summary>
        /// The time in which the rotor <b>must</b> return before a timeout occurs
        /// </summary>
        const int TIMEOUT = 120000; // In milliseconds = 2 minutes

        /// <summary>
        /// Initialize member variables
        /// </summary>
        public FT5000()
        {
            // The port is opened non-exclusive so it can be shared with other users of the same
            // serial port.
            this.exclusive = false;
            IsReadable = true;
        }


        /// <summary>
        /// Dispose exclusive resources
        /// </summary>
        ~FT5000()
        {
            // Stops the rotor only when the port is still open, so a finalizer does not write to a
            // closed port.
            if (pooledPort != null && pooledPort.Library != null &&
                pooledPort.Library.Port.IsOpen)
                Stop();

            if (monitorAiming != null && monitorAiming.IsBusy)
                monitorAiming.CancelAsync();

            if (monitorDirection != null && monitorDirection.IsBusy)
                monitorDirection.CancelAsync();
        }

        /// <summary>
        /// A background worker thread runs continually after setup. This just polls the FT5000 direction
        /// regularly and waits for a response. Then the successful result is updated into
        /// the member variable <see cref="LastDirection"/>
        /// </summary>
        protected override void OnSetup()
        {
            monitorDirection = new BackgroundWorker();
            monitorDirection.WorkerSupportsCancellation = true;

            monitorDirection.DoWork += (s, e) =>                
            {
                for (; ; )
                {
                    if ((s as BackgroundWorker).CancellationPending)
                    {
                        e.Cancel = true;
                        return;
                    }

                    // The sleep comes before the query, so the first heading arrives about one
                    // second after setup.
                    Thread.Sleep(POLLINTERVAL);
                    
                    pooledPort.Library.Write("RO;");
                    string resp = pooledPort.Library.ReadTo(";");
                    // Only complete 9-character replies are accepted, and the heading is
                    // characters 3 to 5; other lengths or a non-numeric heading keep the
                    // previous value.
                    if (resp.Length == 9 && int.TryParse(resp.Substring(3,3), out int heading))
                    {
                        LastDirection = heading;
                    }
                }
            };

            monitorDirection.RunWorkerAsync();
        }

        /// <summary>
        /// Stop rotating immediately
        /// </summary>
        public override void Stop()
        {
            pooledPort.Library.Write("RO0;");
        }

        /// <summary>
        /// Aim to a heading in degrees, 000 - 359. Makes no return if the
        /// intended direction is within the tolerance window. A background 
        /// thread is spawned to monitor the progress of rotation.
        /// </summary>
        /// <param name="deg">The direction in degrees to turn to, 
        /// in the range 0-359, compass increasing in a clockwise direction. 
        /// North is zero degrees.
        /// </param>
        internal override void Aim(double deg)
        {
            // Rounded to whole degrees because LastDirection is an integer.
            int Direction = Convert.ToInt32(Math.Round(deg, 0));

            // A turn still being watched is ended first (its worker sends the stop), so its worker
            // neither stops nor disposes the turn started here.
            if (monitorAiming != null && monitorAiming.IsBusy)
            {
                monitorAiming.CancelAsync();
                while (monitorAiming.IsBusy) Thread.Sleep(50);
            }

            // The sign of delta picks the turning direction; no wrap across north is considered,
            // so 350 to 10 gives -340 and a counter-clockwise turn.
            int delta = Direction - LastDirection;

            // Within 10 degrees no turn command is sent and no monitor is started.
            if (Math.Abs(delta) <= TOLERANCEWINDOW)
            {
                pooledPort.Library.LogComment(string.Format("Turning to {0} from {1}. Difference {2}. Within tolerance window of {3}. Simply returning.", Direction, LastDirection, delta, TOLERANCEWINDOW));
                return;
            }
            else
                if (delta > 0)
                {
                    pooledPort.Library.LogComment(string.Format("Turning CW to {0} from {1}. Difference {2}", Direction, LastDirection, delta));
                    pooledPort.Library.Write("RO2;"); // CW
                    clockwise = true;
                }
                else
                {
                    pooledPort.Library.LogComment(string.Format("Turning CCW to {0} from {1}. Difference {2}", Direction, LastDirection, delta));
                    pooledPort.Library.Write("RO1;"); // CCW
                    clockwise = false;
                }

            // A new worker is made on every aim that needs motion, and it disposes itself when it
            // finishes.
            monitorAiming = new BackgroundWorker();
            monitorAiming.WorkerSupportsCancellation = true;

            monitorAiming.DoWork += (s, e) =>
                {
                    var timeout = new Stopwatch();
                    timeout.Start();

                    for (; ; )                    
                    {
                        // Any exit path issues Stop, so the rotor never keeps turning after 2
                        // minutes or after a cancel.
                        if ((s as BackgroundWorker).CancellationPending ||
                            timeout.ElapsedMilliseconds >= TIMEOUT)
                        {
                            Stop();
                            e.Cancel = true;
                            monitorAiming.Dispose();
                            return;
                        }

                        Thread.Sleep(POLLINTERVAL);

                        pooledPort.Library.LogComment(
                            string.Format("monitorAiming.DoWork: Direction={0}, LastDirection={1}.", 
                            Direction, LastDirection));

                        // This is the normal finish: the heading is within 10 degrees of the
                        // target.
                        if (Math.Abs(Direction - LastDirection) <= TOLERANCEWINDOW)
                            break;

                        // Passing the target in the turning direction also ends the turn, so the
                        // loop ends even if a poll skips over the tolerance window.
                        if (clockwise)
                        {
                            if (LastDirection >= Direction) // Must be a multi-rotation direction
                                break;
                        }
                        else
                            if (LastDirection < Direction) // Must be a multi-rotation direction                          
                                break;
                    }

                    Stop();
                    e.Cancel = true;
                    monitorAiming.Dispose();
                    return;
                };

            monitorAiming.RunWorkerAsync();

            return;
        }

        /// <summary>
        /// Get last reported direction of rotor
        /// </summary>
        /// <returns><see cref="LastDirection"/></returns>
        protected override double? _Read()
        {
            // No serial traffic here; this returns up to one poll interval old data from the
            // monitor worker.
            return LastDirection;
        }

    }
}
