namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.IO.Ports;
    using System.Runtime.InteropServices;

    /// <summary>
    /// An EasyRotor is steered like a DCU-1.
    /// Direction commands are of the form: separate from next command by &lt;enter&gt;
    /// AP1abc; --> Turn to abc degrees
    /// AM1;    --> Start moving to direction in AP1 command
    /// The direction is read back with AI1;
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("DF3B022E-CA8D-42EF-A397-E639C33DA82C")]
    [ComVisible(true)]
    public class EasyRotor : HyGain_DCU1
    {
        /// <summary>
        /// The reply is read as exactly four characters, and the first one is skipped before the
        /// number is parsed.
        /// </summary>
        protected override double? _Read()
        {
            // Stale bytes are dropped first so the four characters read belong to this query.
            pooledPort.Library.DiscardInbuffer();
            pooledPort.Library.Write("AI1;");
            string buf = pooledPort.Library.ReadWait(4);
            if (buf.Length != 4)
                return null;
            double? ret = null;
            try
            {
                // A reply that is not numeric leaves ret null, which the base treats as an
                // unreadable heading.
                ret = Convert.ToDouble(buf.Substring(1));
            }
            catch
            {
            }
            return ret;
        }
    }
}
