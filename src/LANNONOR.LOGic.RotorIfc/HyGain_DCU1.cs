/*
 * Steers a DCU-1 rotator over the pooled serial port: Aim sets a position and then starts the
 * move, Stop sends a lone semicolon, and _Read queries and parses the three-character heading
 * reply.
 */
namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.IO.Ports;
    using System.Runtime.InteropServices;
    using System.Threading;


    /// <summary>
    /// Class for controlling HyGain DCU-1 rotators
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("BC837F1D-6C72-49EA-B09D-213E4F62D293")]
    [ComVisible(true)]
    public class HyGain_DCU1 : RotorBase
    {
        public HyGain_DCU1()
            : base()
        {
            this.IsReadable = true;
        }

        /// <summary>
        /// A Hy-Gain DCU-1 steers to direction specified in its syntax not very logically.
        /// </summary>
        internal override void Aim(double deg)
        {
            // The degrees are rounded and zero-padded to three digits, so 7.6 becomes "AP1008;".
            this.pooledPort.Library.Write(string.Format("AP1{0:000};",
                (int)Math.Round(deg, 0)));

            Thread.Sleep(200);
            this.pooledPort.Library.Write("AM1;");
        }


        /// <summary>
        /// Stop rotation immediately
        /// </summary>
        public override void Stop()
        {
            this.pooledPort.Library.Write(";");
        }

        protected override double? _Read()
        {
            // Stale bytes are dropped so that the reply read below answers only this query.
            pooledPort.Library.DiscardInbuffer();            

            pooledPort.Library.Write("AI1;");

            string buf =
            pooledPort.Library.ReadTo(";");

            // Any reply that is not exactly three characters gives null, which Read turns into
            // -999 and polling skips.
            if (buf.Length != 3)
                return null;

            double? ret = null;

            try
            {
                ret = Convert.ToDouble(buf);
            }
            catch
            {
            }

            return ret;
        }
    }
}
